' Provides the business-layer entry points for integration type records (TipoIntegracaoBO),
' sitting between callers and the data access object supplied by FabricaDeDados. Each public
' method opens the shared BancoDeDados connection, runs _acessoPermitido, then either reads rows
' through the DAL into new BO objects or hands the BO this connection with DefinirBDados and calls
' its own _salvar, _incluir, _alterar or _excluir. A Finally block then closes the connection, on
' success and on error alike. The Friend methods _consultar and _obter do the same reads but never
' open or close the connection, so their caller must already hold it open. Batch saves and deletes
' run inside a new TransactionScope, so each batch is committed or rolled back as a whole.
Imports BriviLio.Valor.Comum

Public Class TipoIntegracaoBP
    ''' <summary>
    ''' This connection object is shared by every method and is passed to each BO this class creates
    ''' or saves, so the BOs work on the same connection as this class.
    ''' </summary>
    Dim _BDados As BancoDeDados
    Dim _usuarioVO As UsuarioVO

    Sub New()

        ' Throws on purpose, so every instance must be built through one of the constructors below
        ' that supply a module or an existing connection.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoIntegracaoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built with an empty second argument. A module
    ''' value not listed in the cases leaves _BDados as Nothing, while _usuarioVO is still stored.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Geral
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Geral, "")
            Case Comum.Enumerador.ModuloSistema.ClienteValor8
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ClienteValor8, "")
            Case Comum.Enumerador.ModuloSistema.Expedicao
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Expedicao, "")
            Case Comum.Enumerador.ModuloSistema.Pedidos
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Pedidos, "")
            Case Comum.Enumerador.ModuloSistema.Producao
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Producao, "")
            Case Comum.Enumerador.ModuloSistema.EstoqueMPPP
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.EstoqueMPPP, "")
            Case Comum.Enumerador.ModuloSistema.IntegracaoValor10
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.IntegracaoValor10, "")
            Case Enumerador.ModuloSistema.IntegracaoTotvsRMEvtenor
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.IntegracaoTotvsRMEvtenor, "")
            Case Enumerador.ModuloSistema.IntegracaoTotvsRMSyleTor_ObnoRex
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.IntegracaoTotvsRMSyleTor_ObnoRex, "")
            Case Enumerador.ModuloSistema.IntegracaoTotvsRMDalvoLio
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.IntegracaoTotvsRMDalvoLio, "")
        End Select
        Me._usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one, so this instance
    ''' opens, closes and reads through the caller's connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Informa o andamento do processo
    ''' </summary>
    ''' <param name="DsAndamento">Descrição do andamento do processo</param>
    Public Event AndamentoTipoIntegracao(ByVal DsAndamento As String)

    ''' <summary>
    ''' Retorna uma lista com os TipoIntegracaos, conforme o código enviado
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do TipoIntegracao a pesquisar</param>
    ''' <returns>List(Of TipoIntegracaoBO).</returns>
    Public Function Consultar(Optional ByVal CdTipoIntegracao As Integer = 0) As List(Of TipoIntegracaoBO)
        ' The DAL comes from the factory on every call, not from a field, so no DAL state carries
        ' over between calls.
        Dim TipoIntegracaoDAL As ITipoIntegracaoDAL = FabricaDeDados.FabricarTipoIntegracaoDAL
        Dim ResultTipoIntegracao As Common.DbDataReader = Nothing
        Dim ListaTipoIntegracao As New List(Of TipoIntegracaoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario using BDados.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ResultTipoIntegracao = TipoIntegracaoDAL._consultar(Me.BDados, CdTipoIntegracao)
            Do While ResultTipoIntegracao.Read
                Dim TipoIntegracaoBO As New TipoIntegracaoBO(Me.BDados)
                With TipoIntegracaoBO
                    ' Each column is checked for DBNull and falls back to a default: 0 for the
                    ' integers, an empty string for the text and False for the flag. For example,
                    ' a row with Ds_TipoIntegracao null and No_CheckSum 17 yields DsTipoIntegracao
                    ' "" and NoCheckSum 17.
                    If ResultTipoIntegracao("Cd_TipoIntegracao") IsNot DBNull.Value Then
                        .CdTipoIntegracao = CInt(ResultTipoIntegracao("Cd_TipoIntegracao"))
                    Else
                        .CdTipoIntegracao = 0
                    End If
                    If ResultTipoIntegracao("Ds_TipoIntegracao") IsNot DBNull.Value Then
                        .DsTipoIntegracao = CStr(ResultTipoIntegracao("Ds_TipoIntegracao"))
                    Else
                        .DsTipoIntegracao = String.Empty
                    End If
                    If ResultTipoIntegracao("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(ResultTipoIntegracao("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If ResultTipoIntegracao("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(ResultTipoIntegracao("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Each row gives a separate BO bound to BDados. When no rows come back, the loop
                ' never runs and an empty list is returned, not Nothing.
                ListaTipoIntegracao.Add(TipoIntegracaoBO)
            Loop
        Catch ex As Exception
            ' Rethrowing with Throw ex resets the stack trace to this line. The Finally below
            ' still runs first.
            Throw ex
        Finally
            ' The connection is closed before the reader, and this runs on both the success path
            ' and the error path. The Nothing check covers a permission failure that happens
            ' before the reader is assigned.
            Me.BDados.FecharConexao()
            If ResultTipoIntegracao IsNot Nothing Then
                ResultTipoIntegracao.Close()
            End If
        End Try

        Return ListaTipoIntegracao
    End Function

    ''' <summary>
    ''' Retorna o tipos detalhado conforme código da TipoIntegracao a pesquisar
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código da TipoIntegracao a pesquisar</param>
    ''' <returns>TipoIntegracaoBO.</returns>
    Public Function Obter(ByRef CdTipoIntegracao As Integer) As TipoIntegracaoBO
        ' A code of 0 is rejected before any connection is opened. Because the parameter is ByRef,
        ' the caller's variable is passed by reference, although this method does not assign it.
        If CdTipoIntegracao = 0 Then
            Throw New Exception("Erro na consulta da TipoIntegracao, não foi informado o código para pesquisa")
        End If
        Dim TipoIntegracaoDAL As ITipoIntegracaoDAL = FabricaDeDados.FabricarTipoIntegracaoDAL
        ' A reference local starts as Nothing in VB, so the Finally check is still valid when the
        ' permission check throws before this is assigned.
        Dim ResultTipoIntegracao As Common.DbDataReader
        Dim TipoIntegracao As TipoIntegracaoBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ResultTipoIntegracao = TipoIntegracaoDAL._obter(Me.BDados, CdTipoIntegracao)

            ' Only the first row is read, with the same null defaults as Consultar. When the DAL
            ' returns no row, the method returns Nothing.
            If ResultTipoIntegracao.Read Then
                Dim TipoIntegracaoBO As New TipoIntegracaoBO(Me.BDados)
                With TipoIntegracaoBO
                    If ResultTipoIntegracao("Cd_TipoIntegracao") IsNot DBNull.Value Then
                        .CdTipoIntegracao = CInt(ResultTipoIntegracao("Cd_TipoIntegracao"))
                    Else
                        .CdTipoIntegracao = 0
                    End If
                    If ResultTipoIntegracao("Ds_TipoIntegracao") IsNot DBNull.Value Then
                        .DsTipoIntegracao = CStr(ResultTipoIntegracao("Ds_TipoIntegracao"))
                    Else
                        .DsTipoIntegracao = String.Empty
                    End If
                    If ResultTipoIntegracao("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(ResultTipoIntegracao("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If ResultTipoIntegracao("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(ResultTipoIntegracao("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                TipoIntegracao = TipoIntegracaoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If ResultTipoIntegracao IsNot Nothing Then
                ResultTipoIntegracao.Close()
            End If
        End Try

        Return TipoIntegracao
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados. It expects the caller,
    ''' typically one sharing this connection through the Friend constructor, to have it open
    ''' already. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoIntegracao As Integer = 0) As List(Of TipoIntegracaoBO)
        Dim TipoIntegracaoDAL As ITipoIntegracaoDAL = FabricaDeDados.FabricarTipoIntegracaoDAL
        Dim ResultTipoIntegracao As Common.DbDataReader = Nothing
        Dim ListaTipoIntegracao As New List(Of TipoIntegracaoBO)
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ResultTipoIntegracao = TipoIntegracaoDAL._consultar(Me.BDados, CdTipoIntegracao)
            Do While ResultTipoIntegracao.Read
                Dim TipoIntegracaoBO As New TipoIntegracaoBO(Me.BDados)
                With TipoIntegracaoBO
                    If ResultTipoIntegracao("Cd_TipoIntegracao") IsNot DBNull.Value Then
                        .CdTipoIntegracao = CInt(ResultTipoIntegracao("Cd_TipoIntegracao"))
                    Else
                        .CdTipoIntegracao = 0
                    End If
                    If ResultTipoIntegracao("Ds_TipoIntegracao") IsNot DBNull.Value Then
                        .DsTipoIntegracao = CStr(ResultTipoIntegracao("Ds_TipoIntegracao"))
                    Else
                        .DsTipoIntegracao = String.Empty
                    End If
                    If ResultTipoIntegracao("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(ResultTipoIntegracao("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If ResultTipoIntegracao("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(ResultTipoIntegracao("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaTipoIntegracao.Add(TipoIntegracaoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If ResultTipoIntegracao IsNot Nothing Then
                ResultTipoIntegracao.Close()
            End If
        End Try

        Return ListaTipoIntegracao
    End Function

    ''' <summary>
    ''' Same as Obter without opening or closing the connection, so it can run inside a caller's
    ''' open connection or transaction. It still rejects a code of 0 and returns Nothing when no row
    ''' is found.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoIntegracao As Integer) As TipoIntegracaoBO
        If CdTipoIntegracao = 0 Then
            Throw New Exception("Erro na consulta da TipoIntegracao, não foi informado o código para pesquisa")
        End If
        Dim TipoIntegracaoDAL As ITipoIntegracaoDAL = FabricaDeDados.FabricarTipoIntegracaoDAL
        Dim ResultTipoIntegracao As Common.DbDataReader
        Dim TipoIntegracao As TipoIntegracaoBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ResultTipoIntegracao = TipoIntegracaoDAL._obter(Me.BDados, CdTipoIntegracao)

            If ResultTipoIntegracao.Read Then
                Dim TipoIntegracaoBO As New TipoIntegracaoBO(Me.BDados)
                With TipoIntegracaoBO
                    If ResultTipoIntegracao("Cd_TipoIntegracao") IsNot DBNull.Value Then
                        .CdTipoIntegracao = CInt(ResultTipoIntegracao("Cd_TipoIntegracao"))
                    Else
                        .CdTipoIntegracao = 0
                    End If
                    If ResultTipoIntegracao("Ds_TipoIntegracao") IsNot DBNull.Value Then
                        .DsTipoIntegracao = CStr(ResultTipoIntegracao("Ds_TipoIntegracao"))
                    Else
                        .DsTipoIntegracao = String.Empty
                    End If
                    If ResultTipoIntegracao("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(ResultTipoIntegracao("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If ResultTipoIntegracao("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(ResultTipoIntegracao("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                TipoIntegracao = TipoIntegracaoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If ResultTipoIntegracao IsNot Nothing Then
                ResultTipoIntegracao.Close()
            End If
        End Try

        Return TipoIntegracao
    End Function

    ''' <summary>
    ''' Grava o TipoIntegracao na base de dados
    ''' </summary>
    ''' <param name="TipoIntegracaoBO">TipoIntegracao que será gravado o registro</param>
    Public Sub Salvar(ByRef TipoIntegracaoBO As List(Of TipoIntegracaoBO))
        Try
            Me.BDados.AbrirConexao()
            ' The permission check runs on its own short-lived connection, which is closed again
            ' before the transaction scope starts, so the check happens outside the transaction.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' RequiresNew always starts a fresh transaction, even if the caller already has one.
            ' If any _salvar throws, Complete is skipped and disposing the scope rolls back the
            ' whole batch.
            Using controle As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the scope, so the saves run while the new
                ' ambient transaction is current.
                Me.BDados.AbrirConexao()
                For Each NovoTipoIntegracao As TipoIntegracaoBO In TipoIntegracaoBO
                    ' Only items whose FoiAtualizado is True are saved. For example, a list of
                    ' three items with one marked as changed results in a single _salvar call.
                    ' Unchanged items are not given this connection.
                    If NovoTipoIntegracao.FoiAtualizado Then
                        NovoTipoIntegracao.DefinirBDados(Me.BDados)
                        NovoTipoIntegracao._salvar()
                    End If
                Next
                ' Complete is reached only after every changed item has been saved, and the commit
                ' happens when the Using block disposes the scope.
                controle.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope. It also runs when the permission
            ' check fails, where the connection from the check is still open.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Grava o TipoIntegracao na base de dados
    ''' </summary>
    ''' <param name="TipoIntegracaoBO">TipoIntegracao que será gravado o registro</param>
    Public Sub Salvar(ByRef TipoIntegracaoBO As TipoIntegracaoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' Single-item save with the same pattern as the list version: a separate permission
            ' check, then a RequiresNew scope. Here the item is saved without looking at
            ' FoiAtualizado.
            Using controle As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TipoIntegracaoBO.DefinirBDados(Me.BDados)
                TipoIntegracaoBO._salvar()
                controle.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Retorna um objeto do TipoIntegracaoBO Vazio
    ''' </summary>
    ''' <returns>TipoIntegracaoBO.</returns>
    Public Function Novo() As TipoIntegracaoBO
        ' Checks Alterar permission and returns an empty BO already bound to BDados. The
        ' connection is closed in Finally after the return value has been built, so the BO holds a
        ' closed connection until a save method opens it again.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TipoIntegracaoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inclui um novo registro de TipoIntegracao na base de dados.
    ''' </summary>
    ''' <param name="TipoIntegracao">O TipoIntegracao.</param>
    ''' <returns>Codigo do TipoIntegracao Gerado.</returns>
    Public Function Incluir(ByRef TipoIntegracao As TipoIntegracaoBO) As Integer
        ' Incluir uses no TransactionScope. The value returned is whatever the BO's _incluir
        ' returns, which is documented as the generated code. The connection is closed afterwards
        ' even on a normal return.
        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoIntegracao.DefinirBDados(Me.BDados)
            Return TipoIntegracao._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Altera o registro de TipoIntegracao na base de dados
    ''' </summary>
    ''' <param name="TipoIntegracao">TipoIntegracao que será alterado o registro</param>
    Public Sub Alterar(ByRef TipoIntegracao As TipoIntegracaoBO)
        ' Like Incluir, this runs without a transaction scope and depends on the BO's own
        ' _alterar, with this class only providing the open connection and the permission check.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TipoIntegracao.DefinirBDados(Me.BDados)
            TipoIntegracao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exlcui o registro de TipoIntegracao da base de dados
    ''' </summary>
    ''' <param name="TipoIntegracaoBO">Lista de TipoIntegracao que será excluido o registro</param>
    Public Sub Excluir(ByRef TipoIntegracaoBO As List(Of TipoIntegracaoBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            ' Unlike the batch Salvar, every item in the list is deleted, with no FoiAtualizado
            ' filter. A failure on any item rolls back the deletes already made in this scope.
            Using controle As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each ExcluirTipoIntegraccao As TipoIntegracaoBO In TipoIntegracaoBO
                    ExcluirTipoIntegraccao.DefinirBDados(Me.BDados)
                    ExcluirTipoIntegraccao._excluir()
                Next
                controle.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exlcui o registro de TipoIntegracao da base de dados
    ''' </summary>
    ''' <param name="TipoIntegracaoBO">TipoIntegracao que será excluido o registro</param>
    Public Sub Excluir(ByRef TipoIntegracaoBO As TipoIntegracaoBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            ' Single-item delete using the same RequiresNew scope, so even one delete is committed
            ' only when Complete is reached.
            Using controle As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TipoIntegracaoBO.DefinirBDados(Me.BDados)
                TipoIntegracaoBO._excluir()
                controle.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The five listed method names all yield True. Any other name throws ErroGenericoException
    ''' instead of returning False, so a new caller must pass one of these exact strings.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Loading the user needs BDados, which is why each public caller opens the connection
        ' before calling this method.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return acessoPermitido
    End Function

End Class
